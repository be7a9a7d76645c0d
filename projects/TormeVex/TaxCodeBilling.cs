namespace TormeVex
{
    public class TaxCodeBilling
    {
    }
}
