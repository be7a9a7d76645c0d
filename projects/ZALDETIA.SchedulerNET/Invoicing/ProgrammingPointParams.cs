namespace WeltaRia.ProgrammingPoints
{
    /// <summary>What the shipping charge programming point gets: the application object and the invoice.</summary>
    public class CalculateShippingChargeForInvoice
    {
    }
}
