namespace TormeVex.Quotation
{
    public class DisplayFieldMetaData
    {
    }
}
