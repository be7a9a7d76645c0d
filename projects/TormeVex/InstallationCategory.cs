namespace TormeVex
{
    public class InstallationCategory
    {
    }
}
