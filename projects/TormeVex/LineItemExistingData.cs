namespace TormeVex
{
    public class LineItemExistingData
    {
    }
}
