namespace TormeVex
{
    public class LineItemMasterReorderDetails
    {
    }
}
