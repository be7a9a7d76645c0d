namespace TormeVex
{
    public class LineItemMasterLineNumbers
    {
    }
}
