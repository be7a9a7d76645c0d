namespace TormeVex
{
    public class BraberenView
    {
    }
}
