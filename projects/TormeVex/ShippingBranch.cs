namespace TormeVex
{
    public class ShippingBranch
    {
    }
}
