namespace TormeVex
{
    public class QuoteHeaderExpandableField
    {
    }
}
