using System;
using TormeVex;

namespace ZALDETIA.IDataAccess
{
    /// <summary>What the customer's programming points (CydeTro) ask of the quote store: a client's billing, discounts, shipping methods and sales people.</summary>
    public partial interface IDataAccess
    {
        Clients GetClientBilling(Guid ClientID);
        DiscountInfoList GetDiscountsForClient(Guid ClientID, DateTime EffectiveDate);
        DiscountsList GetAllDiscounts();
        ShippingMethodList GetShippingMethods(Guid? ClientShippingID, bool OnlyVisibleToConsumer);
        SalesRepList GetSalesPeople(Guid? ClientID);
    }
}
