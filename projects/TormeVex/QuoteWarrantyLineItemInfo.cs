namespace TormeVex
{
    public class QuoteWarrantyLineItemInfo
    {
    }
}
