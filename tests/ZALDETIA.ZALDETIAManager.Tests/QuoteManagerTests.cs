using System;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.IDataAccess;

namespace ZALDETIA.ZALDETIAManager.Tests
{
    public class QuoteManagerTests
    {
        /// <summary>The server database, where someone holds each quote's lock.</summary>
        private class LockedServer : ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL
        {
            public LockReason Reason;
            public override bool LockQuoteExclusive(Guid quoteID, Guid userID) { return false; }
            public override LockReason QuoteLocked(Guid quoteID) { return Reason; }
        }

        /// <summary>SimpleQuoteOperations tells the user who holds the lock from the status the load gives.</summary>
        [Theory]
        [InlineData(LockReason.ServerProcessing, QuoteManager.LoadQuoteStatus.LockedForProcessing)]
        [InlineData(LockReason.ForMe, QuoteManager.LoadQuoteStatus.LockedByThisUser)]
        [InlineData(LockReason.Locked, QuoteManager.LoadQuoteStatus.LockedByAnotherUser)]
        public void ALockedQuoteOnTheServerLoadsWithTheStatusOfWhoHoldsIt(LockReason reason, QuoteManager.LoadQuoteStatus expected)
        {
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid() };
            bool fileNotFound;

            QuoteManager.LoadQuoteStatus status = new QuoteManager(new LockedServer { Reason = reason })
                .Load(ref quote, new LineLoadingOptions { CheckLocking = true }, out fileNotFound);

            Assert.Equal(expected, status);
        }

        /// <summary>The server database, whose lock is taken but whose quote can't be read (no connection).</summary>
        private class UnreachableServer : ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL
        {
            public bool Unlocked;
            public override bool LockQuoteExclusive(Guid quoteID, Guid userID) { return true; }
            public override void UnlockQuote(Guid quoteID, Guid userID) { Unlocked = true; }
        }

        /// <summary>A load that throws (the caller shows the error) gives the lock back, or the next open finds the quote locked by this user.</summary>
        [Fact]
        public void AQuoteWhoseLoadThrowsIsUnlocked()
        {
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid() };
            bool fileNotFound;
            UnreachableServer server = new UnreachableServer();

            Assert.ThrowsAny<Exception>(() => new QuoteManager(server).Load(ref quote, new LineLoadingOptions { CheckLocking = true }, out fileNotFound));

            Assert.True(server.Unlocked);
        }
    }
}
