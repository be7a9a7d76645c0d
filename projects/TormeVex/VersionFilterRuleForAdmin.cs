namespace TormeVex
{
    public class VersionFilterRuleForAdmin
    {
    }
}
