namespace TormeVex.Quotation
{
    /// <summary>A line item under a line item master.</summary>
    public class clsLineItem
    {
    }
}
