namespace TormeVex.Inventory
{
    public class Vendor
    {
    }
}
