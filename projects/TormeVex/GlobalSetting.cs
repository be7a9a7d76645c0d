namespace TormeVex
{
    public class GlobalSetting
    {
    }
}
