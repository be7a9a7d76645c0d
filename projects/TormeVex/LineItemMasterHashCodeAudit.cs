namespace TormeVex
{
    public class LineItemMasterHashCodeAudit
    {
    }
}
