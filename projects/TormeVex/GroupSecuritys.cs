namespace TormeVex
{
    public class GroupSecuritys
    {
    }
}
