namespace TormeVex
{
    public class GlobalSettings
    {
    }
}
