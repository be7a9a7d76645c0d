namespace TormeVex
{
    public class PKTestTemplate
    {
    }
}
