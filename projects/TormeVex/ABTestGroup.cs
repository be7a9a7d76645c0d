namespace TormeVex
{
    public class ABTestGroup
    {
    }
}
