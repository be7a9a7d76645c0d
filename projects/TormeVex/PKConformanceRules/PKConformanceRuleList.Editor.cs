namespace TormeVex.PKConformanceRules
{
    public partial class PKConformanceRuleList
    {
        /// <summary>Sets every rule's run status, e.g. back to NotRun before a new run.</summary>
        public void SetRuleRunStatus(RuleRunStatuses status)
        {
            foreach (PKConformanceRule rule in this)
                rule.RunStatus = status;
        }
    }
}
