namespace TormeVex.DealerVendor
{
    public class DealerVendorDefinition
    {
    }
}
