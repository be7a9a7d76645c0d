namespace TormeVex
{
    public enum ShippingInfoTypes
    {
    }
}
