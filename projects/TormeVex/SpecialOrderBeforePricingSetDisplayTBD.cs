namespace TormeVex
{
    /// <summary>Whether a special-order unit whose price is not set yet shows T.B.D. and stays out of the totals.</summary>
    public enum SpecialOrderBeforePricingSetDisplayTBD
    {
        Disabled = 0,
        Enabled
    }
}
