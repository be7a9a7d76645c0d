namespace TormeVex
{
    public class LineItemMasterHashCode
    {
    }
}
