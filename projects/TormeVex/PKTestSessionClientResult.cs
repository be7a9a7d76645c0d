namespace TormeVex
{
    public class PKTestSessionClientResult
    {
    }
}
