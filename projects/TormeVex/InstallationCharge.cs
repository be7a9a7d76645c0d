namespace TormeVex
{
    public class InstallationCharge
    {
    }
}
