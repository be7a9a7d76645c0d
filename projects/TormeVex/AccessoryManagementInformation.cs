namespace TormeVex
{
    public class AccessoryManagementInformation
    {
    }
}
