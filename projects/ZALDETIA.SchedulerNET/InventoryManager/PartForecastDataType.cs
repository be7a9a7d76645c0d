namespace ZALDETIA.InventoryManager
{
    /// <summary>
    /// SalesOrder aliases Consumed (0) and PO aliases Purchased (1), so each pair compares equal.
    /// </summary>
    public enum PartForecastDataType : byte
    {
        Consumed,
        Purchased,
        InternalRequisition,
        SalesOrder = Consumed,
        PO = Purchased
    }
}
