/*
 * Eight ways to send a purchase order, numbered 0 to 7 in the order they are declared.
 */
namespace TormeVex.Purchasing
{
    public enum POFaxEmailMethods
    {
        Email,
        InternetFax,
        NoFax,
        NoFaxWithVendorIntegration,
        None,
        NotSpecified,
        PrintPurchaseOrder,
        PrintWithVendorIntegration
    }
}
