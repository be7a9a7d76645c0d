namespace TormeVex
{
    public class VersionFilterRuleForStoreView
    {
    }
}
