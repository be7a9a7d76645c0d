namespace TormeVex
{
    public class TaxCodeBillingComparer
    {
    }
}
