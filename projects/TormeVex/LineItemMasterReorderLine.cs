namespace TormeVex
{
    public class LineItemMasterReorderLine
    {
    }
}
