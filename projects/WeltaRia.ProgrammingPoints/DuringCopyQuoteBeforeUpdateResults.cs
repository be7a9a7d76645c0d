namespace WeltaRia.ProgrammingPoints
{
    /// <summary>
    /// What the hook during a copy decides: whether the line update is skipped, whether the price
    /// override form is left out, and whether the latest product knowledge is used (null: the host decides).
    /// </summary>
    public class DuringCopyQuoteBeforeUpdateResults : SkipUpdatePKResults
    {
        public bool HidePriceOverrideForm { get; set; }
        public bool? UseLatestPK { get; set; }
    }
}
