namespace TormeVex
{
    public class LineItemMasterHistory
    {
    }
}
