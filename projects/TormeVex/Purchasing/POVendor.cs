namespace TormeVex.Purchasing
{
    public class POVendor
    {
    }
}
