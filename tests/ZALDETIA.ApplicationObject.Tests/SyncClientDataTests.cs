using System;
using System.Diagnostics;
using System.Threading;
using Xunit;

namespace ZALDETIA.ApplicationObject.Tests
{
    /// <summary>The client's extra fields synced after a quote's threaded load (SimpleQuoteOperations).</summary>
    public class SyncClientDataTests
    {
        /// <summary>The server database, unreachable (no connection string), telling when it is asked.</summary>
        private class UnreachableServer : ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL
        {
            public readonly ManualResetEvent Asked = new ManualResetEvent(false);

            public override string GetClientExtraField(Guid ClientID, int Field)
            {
                Asked.Set();
                return base.GetClientExtraField(ClientID, Field);
            }
        }

        /// <summary>Tells when the sync's thread has traced the failure it caught.</summary>
        private class SyncTrace : TraceListener
        {
            public readonly ManualResetEvent Caught = new ManualResetEvent(false);

            public override void Write(string message) { }

            public override void WriteLine(string message)
            {
                if (message.StartsWith("SyncClientData: "))
                    Caught.Set();
            }
        }

        [Fact]
        public void AThreadedSyncWhoseServerFails_LeavesTheProgramRunning()
        {
            UnreachableServer server = new UnreachableServer();
            SyncTrace trace = new SyncTrace();
            Trace.Listeners.Add(trace);
            try
            {
                new clsApplicationObject { RemoteDataAccessSQL = server }.SyncClientData(Guid.NewGuid(), true);
                Assert.True(server.Asked.WaitOne(10000));
                // An exception the sync's thread let go would end this process before its catch traced it.
                Assert.True(trace.Caught.WaitOne(10000));
            }
            finally
            {
                Trace.Listeners.Remove(trace);
            }
        }
    }
}
