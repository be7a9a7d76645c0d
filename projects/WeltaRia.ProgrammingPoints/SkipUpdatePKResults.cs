namespace WeltaRia.ProgrammingPoints
{
    /// <summary>What a hook before a line update decides: whether the update of the lines to the latest product knowledge is skipped.</summary>
    public class SkipUpdatePKResults
    {
        public bool SkipUpdatePK { get; set; }
    }
}
