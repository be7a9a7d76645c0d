namespace TormeVex.PKConformanceRules
{
    /// <summary>How a conformance rule's run ended; the editor's data access records only Passed and Failed runs, as a byte; 045, 172 and 239 name them Success and Fail (239 also Failure); 239's run marks the rule being run Processing.</summary>
    public enum RuleRunStatuses : byte
    {
        NotRun,
        Passed,
        Failed,
        Processing,
        Success = Passed,
        Fail = Failed,
        Failure = Failed,
    }
}
