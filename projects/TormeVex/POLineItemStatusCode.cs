namespace TormeVex
{
    public class POLineItemStatusCode
    {
    }
}
