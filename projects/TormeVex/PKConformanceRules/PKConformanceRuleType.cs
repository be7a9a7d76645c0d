namespace TormeVex.PKConformanceRules
{
    /// <summary>
    /// The system's own conformance rules, by rule ID (the unit-test tools' UnitTestStatic keeps only these). No
    /// part gives their IDs: they are numbered in the order the code names them.
    /// </summary>
    public enum PKConformanceRuleType
    {
        Current_Leadtime = 1,
        Standard_Materials = 2,
        Weatherproof = 3
    }
}
