namespace TormeVex
{
    public class ABTestCodeCollection
    {
    }
}
