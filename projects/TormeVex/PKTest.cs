namespace TormeVex
{
    public class PKTest
    {
    }
}
