namespace TormeVex
{
    /// <summary>
    /// Which taxes a charge is taxed with by default; stored as an int, in the order the tax code
    /// form lists them (no tax, all, tax 1 only, tax 2 only).
    /// </summary>
    public enum TaxCalculationTypes
    {
        None = 0,
        Both = 1,
        Tax1 = 2,
        Tax2 = 3
    }
}
