/*
 * Flags, one bit each, naming the tables a search must join and whether the join is inner or left.
 * Combine them with |, so Client_Inner | LineItemMaster_Inner is 17.
 */
namespace TormeVex
{
    [System.Flags]
    public enum SqlJoins
    {
        /// <summary>
        /// Zero, meaning no extra join.
        /// </summary>
        None = 0,
        Client_Inner = 1,
        Clients_And_ClientsShipAddresses_Inner = 2,
        CustomerProjectInformation_Left = 4,
        DealerVendorQuotes_Inner = 8,
        LineItemMaster_Inner = 16,
        QuoteBillingAddress_Inner = 32,
        QuoteShippingAddress_Inner = 64,
        QuoteSoldToBillingAddress_Inner = 128,
        QuoteSoldToJobInfoAddress_Inner = 256,
        QuoteSoldToShippingAddress_Inner = 512,
        SalesRep_Inner = 1024,
        Users_Inner = 2048,
        Vendors_2Inner = 4096,
        ZALRINEXProductCategoryToQuote_Left = 8192,
    }
}
