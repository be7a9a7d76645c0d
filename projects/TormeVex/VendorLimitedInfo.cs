namespace TormeVex
{
    public class VendorLimitedInfo
    {
    }
}
