namespace TormeVex
{
    /// <summary>Which taxes a charge is taxed with by default; stored as an int.</summary>
    public enum TaxCalculationTypes
    {
        Both = 1,
        Tax1 = 2,
        Tax2 = 3
    }
}
