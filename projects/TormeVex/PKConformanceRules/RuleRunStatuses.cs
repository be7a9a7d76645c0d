namespace TormeVex.PKConformanceRules
{
    /// <summary>How a conformance rule's run ended; the editor's data access records only Passed and Failed runs, as a byte; 045, 172 and 239 name them Success and Fail.</summary>
    public enum RuleRunStatuses : byte
    {
        NotRun,
        Passed,
        Failed,
        Success = Passed,
        Fail = Failed,
    }
}
