namespace TormeVex
{
    public class BraberenViewDB
    {
    }
}
