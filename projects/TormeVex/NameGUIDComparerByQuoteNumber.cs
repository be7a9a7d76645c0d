namespace TormeVex
{
    public class NameGUIDComparerByQuoteNumber
    {
    }
}
