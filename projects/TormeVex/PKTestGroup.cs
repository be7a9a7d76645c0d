namespace TormeVex
{
    public class PKTestGroup
    {
    }
}
