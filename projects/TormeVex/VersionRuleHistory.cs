namespace TormeVex
{
    public class VersionRuleHistory
    {
    }
}
