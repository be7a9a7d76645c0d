namespace TormeVex
{
    public class LineItemMasterExistingData
    {
    }
}
