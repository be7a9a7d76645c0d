using System;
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

        [Fact]
        public void AThreadedSyncWhoseServerFails_LeavesTheProgramRunning()
        {
            UnreachableServer server = new UnreachableServer();
            new clsApplicationObject { RemoteDataAccessSQL = server }.SyncClientData(Guid.NewGuid(), true);
            Assert.True(server.Asked.WaitOne(10000));
            // An exception the sync's thread let go would end this process here.
            Thread.Sleep(1000);
        }
    }
}
