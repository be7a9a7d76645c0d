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
        Vendor,
        // ZALDETIA.SchedulerNET's purchase order editor types lines and orders made from the item master, and orders of a unit's parts.
        ItemMaster,
        Unit
    }
}
