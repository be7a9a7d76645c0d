using System;
using TormeVex.Quotation;
using WeltaRia;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.IDataAccess;
using ZALDETIA.User;

public class SimpleQuoteOperationsTests
{
    /// <summary>The server database, where the user already holds the quote's lock.</summary>
    private class LockedForMe : ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL
    {
        public override bool LockQuoteExclusive(Guid quoteID, Guid userID) { return false; }
        public override LockReason QuoteLocked(Guid quoteID) { return LockReason.ForMe; }
    }

    /// <summary>
    /// A configuration that names no retail quote calls it a Retail Quote, the ApplicationConfiguration
    /// assembly's own name for it, in the message a locked quote gives.
    /// </summary>
    [Fact]
    public void AQuoteTheUserHoldsIsNamedARetailQuoteWhenTheConfigurationNamesNone()
    {
        clsApplicationObject app = new clsApplicationObject { AppConfig = new clsApplicationConfiguration(), User = new clsUser(), DataAccess = new LockedForMe() };
        SimpleQuoteOperations operations = new SimpleQuoteOperations(app) { DisablePopUps = true };
        clsQuotation quote = new clsQuotation();

        Assert.False(operations.LoadQuote(Guid.NewGuid(), ref quote, new LineLoadingOptions { CheckLocking = true }));
        Assert.Equal("This Retail Quote is being edited by the current user.", operations.LastErrorMessage);
    }
}
