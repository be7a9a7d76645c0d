/*
 * Print choice for purchase order search: Combined is 0 and Individual is 1.
 */
namespace TormeVex.Purchasing
{
    public enum PurchaseOrderSearchPrintType
    {
        Combined,
        Individual
    }
}
