namespace TormeVex.PKConformanceRules
{
    /// <summary>How a conformance rule's run ended; the editor's data access records only Passed and Failed runs, as a byte.</summary>
    public enum RuleRunStatuses : byte
    {
        NotRun,
        Passed,
        Failed,
    }
}
