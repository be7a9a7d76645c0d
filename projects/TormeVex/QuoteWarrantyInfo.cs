namespace TormeVex
{
    public class QuoteWarrantyInfo
    {
    }
}
