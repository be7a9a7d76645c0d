namespace TormeVex.Scheduling
{
    /// <summary>Which shipping details a shipping method asks for; stored as its number.</summary>
    public enum ShippingInfoTypes
    {
    }
}
