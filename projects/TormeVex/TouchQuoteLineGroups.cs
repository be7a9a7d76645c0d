namespace TormeVex
{
    public class TouchQuoteLineGroups
    {
    }
}
