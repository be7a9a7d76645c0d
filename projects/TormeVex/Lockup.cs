namespace TormeVex
{
    public class Lockup
    {
    }
}
