/*
 * No member has an explicit number, so each takes its position from zero: Discount is 0 and Client
 * is 28. Inserting or reordering members shifts every later number. Similar names such as PayTerms
 * and PaymentTerms are separate values.
 */
namespace TormeVex.SeparationMode
{
    /// <summary>The kind of record an ApiMessageQueue row's KeyValue names.</summary>
    public enum ApiMessageKeyType
    {
        Discount,
        ClientContactClient,
        PayTerms,
        ClientTaxCode,
        Discounts2Clients,
        DiscountCode,
        Discount2Client,
        Discounts2ClientsShipAddresses,
        CustomSetupChargeID,
        Promotion,
        QuoteID,
        CreditMemoType,
        CreditMemos,
        GroupUpdate,
        GroupApplication,
        SecuritySetting,
        SalesRep,
        ShippingZone,
        ShippingMethod,
        ClientShipAddress,
        BusinessSegment,
        OrderType,
        FENMEROUserUpdate,
        FENMEROUserToApplication,
        SalesTerritory,
        PaymentTerms,
        ShippingBranch,
        ClientContact,
        Client
    }
}
