namespace TormeVex
{
    public class TouchQuoteProductCategories
    {
    }
}
