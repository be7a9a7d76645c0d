namespace TormeVex
{
    public class PayTerms
    {
    }
}
