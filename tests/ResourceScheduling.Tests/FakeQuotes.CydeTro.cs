using System;
using TormeVex;

namespace ResourceScheduling.Tests
{
    /// <summary>The quote store's members the customer's programming points (CydeTro) ask for; the scheduler's tests use none.</summary>
    internal partial class FakeQuotes
    {
        public Clients GetClientBilling(Guid ClientID) => throw new NotSupportedException();
        public DiscountInfoList GetDiscountsForClient(Guid ClientID, DateTime EffectiveDate) => throw new NotSupportedException();
        public DiscountsList GetAllDiscounts() => throw new NotSupportedException();
        public ShippingMethodList GetShippingMethods(Guid? ClientShippingID, bool OnlyVisibleToConsumer) => throw new NotSupportedException();
        public SalesRepList GetSalesPeople(Guid? ClientID) => throw new NotSupportedException();
    }
}
