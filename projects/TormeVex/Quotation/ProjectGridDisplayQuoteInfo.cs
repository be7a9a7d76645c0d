namespace TormeVex.Quotation
{
    public class ProjectGridDisplayQuoteInfo
    {
    }
}
