namespace TormeVex.Quotation
{
    public class LineItemMetaData
    {
    }
}
