namespace TormeVex.Quotation
{
    /// <summary>The column type ZALDETIA.SchedulerNET.ShippingRevised's shipment editor gives its sales order and line number columns, for its list's
    /// sorter; it holds no members of its own (the sorter compares the master and line numbers as numbers).</summary>
    public class LineItemMasterComparer
    {
    }
}
