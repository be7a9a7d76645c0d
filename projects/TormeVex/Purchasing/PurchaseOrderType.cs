namespace TormeVex.Purchasing
{
    public enum PurchaseOrderType
    {
        All,
        Blanket,
        External,
        Item,
        LeaseCancellation,
        Miscellaneous,
        Repair,
        SpecialOrder,
        SpecialPartsOrder,
        Stock,
        Vendor
    }
}
