namespace TormeVex
{
    public class Applications
    {
    }
}
