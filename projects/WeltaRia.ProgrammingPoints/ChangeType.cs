namespace WeltaRia.ProgrammingPoints
{
    /// <summary>The change an alternate is about to run on its lines.</summary>
    public enum ChangeType
    {
        UpdateLineItems,
        GlobalChanges
    }
}
