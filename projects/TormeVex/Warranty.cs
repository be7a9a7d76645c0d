namespace TormeVex
{
    public class Warranty
    {
    }
}
