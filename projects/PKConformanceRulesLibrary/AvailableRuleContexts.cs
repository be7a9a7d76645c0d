namespace TormeVex.PKConformanceRules
{
    public enum AvailableRuleContexts
    {
    }
}
