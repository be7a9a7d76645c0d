namespace TormeVex
{
    public class QuotePrintHeader
    {
    }
}
