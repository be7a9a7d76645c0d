namespace TormeVex
{
    public class VersionFilterRule
    {
    }
}
