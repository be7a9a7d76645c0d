namespace TormeVex
{
    public class Group
    {
    }
}
