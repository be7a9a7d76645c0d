namespace TormeVex.PKConformanceRules
{
    public class PKConformanceRuleParameter
    {
    }
}
