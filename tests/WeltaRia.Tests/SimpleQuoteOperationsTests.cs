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
    /// <summary>
    /// A save prices the quote as the PK test harness's totals add it up: the lines, the setup charges, the customer's
    /// labor (bucket percent of the customer price and amount, per unit), tax and freight, and the
    /// dealer's taxes and charges.
    /// </summary>
    [Fact]
    public void ASaveTotalsTheSetupChargesLaborAndDealerChargesAsTheHarnessShowsThem()
    {
        clsApplicationObject app = new clsApplicationObject { AppConfig = new clsApplicationConfiguration(), User = new clsUser() };
        clsQuotation quote = new clsQuotation { TotalSalesTax = 7, TotalFreightCharges = 11, TotalDealerTax1 = 2, TotalDealerSH = 4 };
        clsLineItemMaster master = new clsLineItemMaster();
        master.LineItems.Add(new clsLineItem { Quantity = 2, CustomerPrice = 50, CustomerExtendedPrice = 100, DealerExtendedPrice = 60, ListPrice = 70, LaborBucketPct = 0.1f, LaborBucketAmt = 5 });
        quote.AddLineItemMaster(master);
        quote.SetupCharges.Add(new TormeVex.SetupCharge { CustomerPrice = 40, DealerPrice = 30, ListPrice = 45, LaborBucketAmt = 3 });

        SimpleQuoteOperations.UpdatePricesBeforeSave(quote, app);

        Assert.Equal(100 + 40 + 20 + 3 + 7 + 11, quote.TotalCustomerPrice, 6);
        Assert.Equal(60 + 30 + 2 + 4, quote.TotalDealerPrice, 6);
        Assert.Equal(140 + 45, TormeVex.NameValue.Pricing.GetQuoteTotals(quote, app.GetQuotePricingParams(quote)).TotalListPrice, 6);
    }
}
