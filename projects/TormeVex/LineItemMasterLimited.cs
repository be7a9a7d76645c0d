namespace TormeVex
{
    public class LineItemMasterLimited
    {
    }
}
