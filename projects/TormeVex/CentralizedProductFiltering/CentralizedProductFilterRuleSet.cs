namespace TormeVex.CentralizedProductFiltering
{
    /// <summary>The centralized product filter rules of one brand.</summary>
    public class CentralizedProductFilterRuleSet
    {
    }
}
