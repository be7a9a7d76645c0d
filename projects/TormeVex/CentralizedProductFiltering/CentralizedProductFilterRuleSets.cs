namespace TormeVex.CentralizedProductFiltering
{
    public class CentralizedProductFilterRuleSets
    {
    }
}
