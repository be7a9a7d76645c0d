namespace TormeVex.CentralizedProductFiltering
{
    public class CentralizedProductFilterRuleForStoreView
    {
    }
}
