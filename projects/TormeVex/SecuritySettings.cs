namespace TormeVex
{
    public class SecuritySettings
    {
    }
}
