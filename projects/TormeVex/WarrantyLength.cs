namespace TormeVex
{
    public class WarrantyLength
    {
    }
}
