namespace TormeVex
{
    /// <summary>Which taxes a charge is taxed with by default; stored as an int.</summary>
    public enum TaxCalculationTypes
    {
    }
}
