namespace TormeVex
{
    public class StringHelper
    {
    }
}
