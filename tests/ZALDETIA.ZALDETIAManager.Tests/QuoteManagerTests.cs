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
    }
}
