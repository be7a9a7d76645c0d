namespace TormeVex.PKConformanceRules
{
    /// <summary>How a conformance rule's run ended; the editor's data access records only Passed and Failed runs, as a byte; PKTestAutomation, the conformance rules library and the editor name them Success and Fail (the editor also Failure); the editor's run marks the rule being run Processing.</summary>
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
