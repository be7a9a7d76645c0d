namespace TormeVex
{
    public class AllPOLineItemStatusIDsForQuote
    {
    }
}
