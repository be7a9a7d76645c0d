/*
 * This enum has a single member, NoGrouping, whose implicit value is 0.
 */
namespace TormeVex.Purchasing
{
    public enum PurchaseOrderGroupingMethod
    {
        NoGrouping
    }
}
