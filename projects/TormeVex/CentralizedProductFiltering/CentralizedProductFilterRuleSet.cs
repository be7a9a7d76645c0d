namespace TormeVex.CentralizedProductFiltering
{
    public class CentralizedProductFilterRuleSet
    {
    }
}
