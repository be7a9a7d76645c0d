namespace TormeVex
{
    public class PKTestAttribute
    {
    }
}
