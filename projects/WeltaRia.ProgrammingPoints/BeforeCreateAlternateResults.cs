namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// What the hook before an alternate decides: whether the alternate is made at all, and whether
    /// the price override form is left out (its prices are then dropped).
    /// </summary>
    public class BeforeCreateAlternateResults
    {
        public bool IsSuccess { get; set; } = true;
        public bool HidePriceOverrideForm { get; set; }
    }
}
